Imports System.Runtime.CompilerServices


Namespace GHDiamond.Data

    Public Module Extensions

        ''' <summary>
        ''' Nothing or an empty string gives DBNull.Value, anything else the string itself.
        ''' </summary>
        <Extension()>
        Public Function ToParameterValue(ByVal value As String) As Object
            If (String.IsNullOrEmpty(value)) Then Return DBNull.Value

            Return value
        End Function

    End Module

End Namespace
