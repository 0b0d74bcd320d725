' Wraps the synchronous ImportData in a background task, so callers can await the import while
' IsBusy signals that work is running.
Imports DevExpress.Office.History
Imports Models.RechnungsManager
Imports Newtonsoft
Imports NodaTime
Imports Microsoft.CodeAnalysis
Imports System.Xml.Serialization
Imports ViewModels.Verrechnung
Namespace Importe.RechnungsManager
Partial Public Class RechnungsManagerImportViewModel
    Inherits ViewModelBase

    Public Delegate Sub UpdateProgressEventHandler(message As String, done As Integer, total As Integer)

    Public Async Function ImportDataAsync() As Task
        IsBusy = True
        ' Awaiting keeps IsBusy true until ImportData has finished.
        Await Task.Factory.StartNew(Sub() ImportData())
        IsBusy = False


    End Function

End Class
End Namespace
