' Stand-in for Microsoft Word, which the add-in drives late bound and which can't be had here: the
' members the add-in calls. Making the application visible prints its documents' tables to
' standard output, a line a row, cells separated by " | ", a picture shown by its pixel size.
Imports System.Drawing

Namespace Word
<Runtime.InteropServices.ProgId("Word.Application")>
Public Class Application
    Public ReadOnly Property Documents As New Documents

    Public WriteOnly Property Visible As Boolean
        Set(value As Boolean)
            If Not value Then Return
            For Each doc As Document In Documents.Items
                For Each table As Table In doc.Tables.Items
                    For Each row As TableCell() In table.Cells
                        Console.WriteLine(String.Join(" | ", row.Select(Function(cell) cell.Range.ToString())))
                    Next
                Next
            Next
        End Set
    End Property
End Class

Public Class Documents
    Public ReadOnly Items As New List(Of Document)
    Public Function Add() As Document
        Items.Add(New Document)
        Return Items.Last
    End Function
End Class

Public Class Document
    Public ReadOnly Property Range As New Range
    Public ReadOnly Property Tables As New Tables
End Class

Public Class Tables
    Public ReadOnly Items As New List(Of Table)
    Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer) As Table
        Items.Add(New Table(NumRows, NumColumns))
        Return Items.Last
    End Function
End Class

Public Class Table
    Public ReadOnly Cells As TableCell()()
    Public Sub New(rows As Integer, columns As Integer)
        Cells = Enumerable.Range(0, rows).Select(
            Function(r) Enumerable.Range(0, columns).Select(Function(c) New TableCell).ToArray()).ToArray()
    End Sub

    ''' <summary>Row and Column count from 1, as in Word.</summary>
    Public Function Cell(Row As Integer, Column As Integer) As TableCell
        Return Cells(Row - 1)(Column - 1)
    End Function
End Class

Public Class TableCell
    Public ReadOnly Property Range As New Range
End Class

Public Class Range
    Public Property Text As String = ""
    Public ReadOnly Property InlineShapes As New InlineShapes

    Public Overrides Function ToString() As String
        Return Text & String.Concat(InlineShapes.Sizes.Select(Function(s) $"[picture {s.Width}x{s.Height}]"))
    End Function
End Class

Public Class InlineShapes
    Public ReadOnly Sizes As New List(Of Size)

    ''' <summary>Reads the picture at once, as Word embeds it, so the file may go afterwards.</summary>
    Public Sub AddPicture(FileName As String)
        Using picture As Image = Image.FromFile(FileName)
            Sizes.Add(picture.Size)
        End Using
    End Sub
End Class
End Namespace
