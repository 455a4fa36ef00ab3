' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' to be had here. It holds only the members that BriviLia calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            Return Strings.Format(Expression, Style)
        End Function

        ' The arguments joined with tabs.
        Public Function TabLayout(ByVal ParamArray Args() As Object) As String
            Return String.Join(vbTab, Args)
        End Function

    End Module

    ' A string that always holds its fixed number of characters: padded with blanks or cut.
    Public Class FixedLengthString
        Private ReadOnly mLength As Integer
        Private mValue As String

        Public Sub New(ByVal MaxChars As Integer)
            mLength = MaxChars
            Value = ""
        End Sub

        Public Property Value() As String
            Get
                Return mValue
            End Get
            Set(ByVal NewValue As String)
                mValue = Left(NewValue & Space(mLength), mLength)
            End Set
        End Property
    End Class

End Namespace
