' Stand-in for Microsoft.VisualBasic.Compatibility, the VB6 compatibility library, which Mono does
' not have. It holds only the members this program calls; on Windows the real library is
' referenced instead.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' The designer's control array of labels. Nothing is added to it, so it only has to take part
    ''' in the form's initialisation.
    ''' </summary>
    Public Class LabelArray
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Public Sub New(ByVal oContainer As System.ComponentModel.IContainer)
            oContainer.Add(Me)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Module Support
        ''' <summary>
        ''' Returns a copy of the array, so the caller's array and the result share no storage.
        ''' </summary>
        Public Function CopyArray(ByVal oArray As System.Array) As System.Array
            Return CType(oArray.Clone(), System.Array)
        End Function
    End Module

End Namespace
