' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.dll), which is
' not to be had here: only the FixedLengthString members that mdGstString calls.

Namespace VB6

    ''' <summary>
    ''' A VB6 fixed-length string: it starts as MaxChars Chr(0) characters, and a value assigned is
    ''' cut to MaxChars or padded with spaces to MaxChars.
    ''' </summary>
    Public Class FixedLengthString
        Private ReadOnly m_MaxChars As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_MaxChars = MaxChars
            m_Value = New String(Chr(0), MaxChars)
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal NewValue As String)
                If NewValue Is Nothing Then NewValue = ""
                If NewValue.Length > m_MaxChars Then
                    m_Value = NewValue.Substring(0, m_MaxChars)
                Else
                    m_Value = NewValue.PadRight(m_MaxChars)
                End If
            End Set
        End Property
    End Class

End Namespace
