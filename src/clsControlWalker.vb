''' <summary>
''' Lists every control on a form or user control, nested ones included, parents before their
''' children.
''' </summary>
Public Class ClsControlWalker

    Private ReadOnly mcolControls As New List(Of Control)

    Public Sub New(oParent As Control)
        Walk(oParent)
    End Sub

    Private Sub Walk(oParent As Control)
        For Each oControl As Control In oParent.Controls
            mcolControls.Add(oControl)
            Walk(oControl)
        Next
    End Sub

    Public ReadOnly Property Controls As List(Of Control)
        Get
            Return mcolControls
        End Get
    End Property

End Class
