''' <summary>
'''数を数える
''' </summary>
Public NotInheritable Class RowCounter
    ''' <summary>
    ''' Both counts start at 0 and change only through Record and Reset.
    ''' </summary>
    Private m_CorrectCount As Integer
    Private m_ErrorCount As Integer

    Public Sub New()

    End Sub


    Public Function GetPositiveCount() As Integer
        Return m_CorrectCount
    End Function

    Public Function GetNegativeCount() As Integer
        Return m_ErrorCount
    End Function

    ''' <summary>
    ''' True adds one to the positive count and False adds one to the negative count.
    ''' </summary>
    Public Sub Record(ByVal succeeded As Boolean)

        If succeeded = True Then

            m_CorrectCount += 1
        Else
            m_ErrorCount += 1

        End If

    End Sub

    ''' <summary>
    ''' Sets both counts back to 0.
    ''' </summary>
    Public Sub Reset()

        m_CorrectCount = 0
        m_ErrorCount = 0

    End Sub

End Class
