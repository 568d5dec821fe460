Option Explicit On
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports DirectShowLib
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Security.Cryptography
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

End Class
