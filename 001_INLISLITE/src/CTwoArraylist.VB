Public Class CTwoArraylist

    Private FirstValues As ArrayList = New ArrayList
    Private SecondValues As ArrayList = New ArrayList

    Sub New()
        FirstValues.Clear()
        SecondValues.Clear()
    End Sub

    Sub Add(FirstValue As String, SecondValue As Object)
        FirstValues.Add(FirstValue)
        SecondValues.Add(SecondValue)
    End Sub

    Sub Clear()
        FirstValues.Clear()
        SecondValues.Clear()
    End Sub

    ReadOnly Property Count() As Integer
        Get
            Return FirstValues.Count
        End Get
    End Property


    Default ReadOnly Property Item1(Index As Integer) As String
        Get
            Return FirstValues.Item(Index)
        End Get
    End Property

    ReadOnly Property Item2(Index As Integer)
        Get
            Return SecondValues.Item(Index)
        End Get
    End Property

End Class
