' Stand-in for the Windows clipboard, whose picture transfer Mono lacks: the data is kept in
' this process, a picture under DataFormats.Bitmap, for the report code and the Excel stand-in.
Public NotInheritable Class Clipboard
    Private Shared Data As IDataObject

    Public Shared Sub SetDataObject(ByVal data As Object)
        If TypeOf data Is Image Then
            Clipboard.Data = New DataObject(DataFormats.Bitmap, data)
        Else
            Clipboard.Data = New DataObject(data)
        End If
    End Sub

    Public Shared Function GetDataObject() As IDataObject
        Return Data
    End Function
End Class
