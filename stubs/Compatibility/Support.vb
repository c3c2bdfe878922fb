' Stand-in for Microsoft.VisualBasic.Compatibility (not to be had here): CopyArray alone, the one
' member the program calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>
        ''' A shallow copy of the array, of the same element type and bounds; Nothing gives Nothing.
        ''' </summary>
        Public Function CopyArray(ByVal Source As System.Array) As System.Array
            If Source Is Nothing Then Return Nothing
            Return CType(Source.Clone(), System.Array)
        End Function

    End Module

End Namespace
