Public Class CTwoArraylist

    Private str1 As ArrayList = New ArrayList
    Private str2 As ArrayList = New ArrayList

    Sub New()
        str1.Clear()
        str2.Clear()
    End Sub

    Sub Add(FirstValue As String, SecondValue As Object)
        str1.Add(FirstValue)
        str2.Add(SecondValue)
    End Sub

    Sub Clear()
        str1.Clear()
        str2.Clear()
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Return str1.Count
        End Get
    End Property


    Default ReadOnly Property Item1(Index As Integer) As String
        Get
            Return str1.Item(Index)
        End Get
    End Property

    ReadOnly Property Item2(Index As Integer)
        Get
            Return str2.Item(Index)
        End Get
    End Property

End Class
