''' <summary>
''' Hiding members for the strings the part keeps behind numbers. Nothing is decoded: each number
''' stands for itself as decimal text.
''' </summary>
Friend Module CallerChecker

    Public Function tk(ByVal id As Integer) As String
        Return id.ToString()
    End Function

    Public Function GetString(ByVal id As Integer) As String
        Return id.ToString()
    End Function

End Module
