' Stands in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine): only the members the
' client calls. Plain: a report is the file it was loaded from, its text objects, its data and its selection
' formula; nothing is rendered.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Public ReadOnly Property FileName As String = ""
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataSource As Data.DataSet
        Public Property RecordSelectionFormula As String = ""

        Public Sub Load(ByVal filename As String)
            If Not IO.File.Exists(filename) Then Throw New IO.FileNotFoundException("Load report failed.", filename)
            _FileName = filename
        End Sub

        Public Sub SetDataSource(ByVal dataSet As Data.DataSet)
            _DataSource = dataSet
        End Sub

        Public Sub Close()
            _FileName = ""
            _DataSource = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property ReportObjects As New ReportObjects
    End Class

    Public Class ReportObjects
        Inherits Collections.ObjectModel.Collection(Of ReportObject)
    End Class

    Public MustInherit Class ReportObject
        Public Property Name As String = ""
    End Class

    Public Class TextObject
        Inherits ReportObject
        Public Property Text As String = ""
    End Class

End Namespace
