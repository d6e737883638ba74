Imports System
Imports System.Collections

Public Class InputFunctions

    Public Function GetArrayList(ByVal cString As String) As ArrayList
        Dim Arr As New ArrayList()
        Dim i As Integer
        Dim cList() As String

        ' Splits on commas without trimming, so "a, b" yields "a" and " b". An empty string yields
        ' one empty item.
        cList = Split(cString, ",")
        For i = 0 To UBound(cList)
            Arr.Add(cList(i))
        Next i

        GetArrayList = Arr
    End Function

End Class
