Option Strict Off
Option Explicit On

Imports Inventor
Namespace ThumbnailList
''' <summary>
''' Writes the active sheet's parts list into a table of a new Word document, with the thumbnail of
''' each row's part or assembly in the first column. The constructor does the work.
''' </summary>
Public Class ListCreation

    ' The button is enabled only while a sheet is edited, so the document is a drawing.
    Public Sub New(ByVal drawing As DrawingDocument, ByVal button As ButtonDefinition)
        Dim sheet As Sheet = drawing.ActiveSheet
        If sheet.PartsLists.Count = 0 Then
            MsgBox("The active sheet has no parts list.", MsgBoxStyle.Information, button.DisplayName)
            Exit Sub
        End If
        Dim partsList As PartsList = sheet.PartsLists.Item(1)
        Dim columnCount As Integer = partsList.PartsListColumns.Count
        Dim rowCount As Integer = partsList.PartsListRows.Count

        ' Word is late bound, so no Word interop is needed.
        Dim word As Object = CreateObject("Word.Application")
        Dim wordDocument As Object = word.Documents.Add()
        ' A header row and a row per parts list row; column 1 holds the thumbnails.
        Dim table As Object = wordDocument.Tables.Add(wordDocument.Range, rowCount + 1, columnCount + 1)

        table.Cell(1, 1).Range.Text = "Thumbnail"
        For column As Integer = 1 To columnCount
            table.Cell(1, column + 1).Range.Text = partsList.PartsListColumns.Item(column).Title
        Next

        For rowIndex As Integer = 1 To rowCount
            Dim row As PartsListRow = partsList.PartsListRows.Item(rowIndex)
            For column As Integer = 1 To columnCount
                table.Cell(rowIndex + 1, column + 1).Range.Text = row.Item(column).Value
            Next

            ' Opened unseen; its thumbnail goes to Word through a temporary picture file.
            Dim part As Document = g_inventorApplication.Documents.Open(row.ReferencedFiles.Item(1).FullFileName, False)
            Dim pictureFile As String = IO.Path.GetTempFileName()
            Microsoft.VisualBasic.Compatibility.VB6.Support.IPictureDispToImage(part.Thumbnail).Save(pictureFile)
            table.Cell(rowIndex + 1, 1).Range.InlineShapes.AddPicture(pictureFile)
            IO.File.Delete(pictureFile)
        Next

        ' The document is the user's from here on.
        word.Visible = True
    End Sub

End Class
End Namespace
