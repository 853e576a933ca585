' Stand-in for Microsoft Excel ("Excel.Application" through COM), which can't be had here.
' CreateObject finds it by its ProgId in the program's folder. It has only the members that
' the reports call, keeps the sheet, and when it is made visible prints the sheet to standard
' output: each cell with a value, each picture with its cell and size in points, each page break.
Namespace Excel
    <Runtime.InteropServices.ProgId("Excel.Application")> _
    Public Class Application
        Public ReadOnly Workbooks As New Workbooks

        Public Function CentimetersToPoints(ByVal Centimeters As Double) As Double
            Return Centimeters * 72 / 2.54
        End Function

        ''' <summary>
        ''' Setting this to True only prints each book's sheet to standard output and shows no
        ''' window. Excel's Visible shows or hides the application and can also be read.
        ''' </summary>
        Public WriteOnly Property Visible As Boolean
            Set(ByVal value As Boolean)
                If value Then
                    For Each Book As Workbook In Workbooks.Books
                        Book.Sheet.Print()
                    Next
                End If
            End Set
        End Property
    End Class

    Public Class Workbooks
        Friend ReadOnly Books As New List(Of Workbook)

        Public Function Add() As Workbook
            Books.Add(New Workbook)
            Return Books(Books.Count - 1)
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly Sheet As New Worksheet

        ''' <summary>
        ''' The index is ignored and the one sheet is always returned. In Excel the index picks one
        ''' of the book's sheets, and an index that does not exist raises an error.
        ''' </summary>
        Public Function Worksheets(ByVal Index As Object) As Worksheet
            Return Sheet
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Values As New Dictionary(Of String, Object)
        Friend Selected As String = "A1"
        Public ReadOnly Shapes As New Shapes
        Public ReadOnly PageSetup As New PageSetup
        Public ReadOnly HPageBreaks As New HPageBreaks

        Public Function Range(ByVal Address As String) As Range
            Return New Range(Me, Address)
        End Function

        ' Without arguments, all cells of the sheet.
        Public Function Cells(Optional ByVal RowIndex As Object = Nothing, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Return New Range(Me, If(RowIndex Is Nothing, "1:1048576", ColumnIndex & RowIndex))
        End Function

        ' Puts the clipboard's picture at the selected cell as a new shape, 0.75 points a pixel.
        Public Sub PasteSpecial(Optional ByVal Format As Object = Nothing, Optional ByVal Link As Object = Nothing, Optional ByVal DisplayAsIcon As Object = Nothing)
            Dim Data As IDataObject = Global.Clipboard.GetDataObject()
            If Data IsNot Nothing AndAlso Data.GetDataPresent(DataFormats.Bitmap) Then
                Dim Img As Image = Data.GetData(DataFormats.Bitmap)
                Shapes.List.Add(New Shape(Selected, Img.Width * 0.75, Img.Height * 0.75))
            End If
        End Sub

        Friend Sub Print()
            For Each Cell As KeyValuePair(Of String, Object) In Values
                Console.WriteLine("cell" & vbTab & Cell.Key & vbTab & Cell.Value)
            Next
            For Each Pic As Shape In Shapes.List
                Console.WriteLine("picture" & vbTab & Pic.Cell & vbTab & Math.Round(Pic.Width, 2) & vbTab & Math.Round(Pic.Height, 2))
            Next
            For Each Before As String In HPageBreaks.List
                Console.WriteLine("break" & vbTab & Before)
            Next
        End Sub
    End Class

    Public Class Range
        Private ReadOnly Sheet As Worksheet
        Public ReadOnly Address As String
        Public ReadOnly Font As New Font
        Public ColumnWidth As Object
        Public RowHeight As Object

        Friend Sub New(ByVal Sheet As Worksheet, ByVal Address As String)
            Me.Sheet = Sheet
            Me.Address = Address
        End Sub

        ''' <summary>
        ''' The value can only be set here, and it is only recorded for printing. Excel's Value can
        ''' also be read back.
        ''' </summary>
        Public WriteOnly Property Value As Object
            Set(ByVal value As Object)
                Sheet.Values(Address) = value
            End Set
        End Property

        Public Sub [Select]()
            Sheet.Selected = Address
        End Sub
    End Class

    Public Class Font
        Public Size As Object
        Public Name As Object
        Public Bold As Object
    End Class

    Public Class PageSetup
        Public TopMargin As Object
        Public LeftMargin As Object
        Public RightMargin As Object
    End Class

    Public Class HPageBreaks
        Friend ReadOnly List As New List(Of String)

        Public Sub Add(ByVal Before As Range)
            List.Add(Before.Address)
        End Sub
    End Class

    Public Class Shapes
        Friend ReadOnly List As New List(Of Shape)

        Public Function Item(ByVal Index As Object) As Shape
            Return List(Index - 1)
        End Function
    End Class

    Public Class Shape
        Friend ReadOnly Cell As String
        Private ReadOnly OriginalWidth, OriginalHeight As Double
        Public Width, Height As Double

        Friend Sub New(ByVal Cell As String, ByVal Width As Double, ByVal Height As Double)
            Me.Cell = Cell
            OriginalWidth = Width
            OriginalHeight = Height
            Me.Width = Width
            Me.Height = Height
        End Sub

        ' RelativeToOriginalSize True (-1) scales the pasted size, otherwise the present one.
        Public Sub ScaleWidth(ByVal Factor As Double, ByVal RelativeToOriginalSize As Integer, Optional ByVal Scale As Object = Nothing)
            Width = If(RelativeToOriginalSize <> 0, OriginalWidth, Width) * Factor
        End Sub

        Public Sub ScaleHeight(ByVal Factor As Double, ByVal RelativeToOriginalSize As Integer, Optional ByVal Scale As Object = Nothing)
            Height = If(RelativeToOriginalSize <> 0, OriginalHeight, Height) * Factor
        End Sub
    End Class
End Namespace
