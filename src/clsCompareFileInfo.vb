''' <summary>
''' Orders FileInfo objects by last write time, earliest first, for sorts that take an IComparer.
''' </summary>
Public Class clsCompareFileInfo
    Implements IComparer

    Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

        ' Both arguments must be FileInfo objects, or this implicit cast fails at run time.
        Dim info1 As IO.FileInfo = x
        Dim info2 As IO.FileInfo = y

        ' Compare files by their Last Date
        Return Date.Compare(info1.LastWriteTime, info2.LastWriteTime)

    End Function
End Class
