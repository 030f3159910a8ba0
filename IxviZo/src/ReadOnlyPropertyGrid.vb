Imports System.ComponentModel

Public Class ReadOnlyPropertyGrid
    Inherits PropertyGrid
    ''' <summary>
    ''' Property for making the PropertyGrid Read Only
    ''' </summary>
    Public Property [ReadOnly]() As Boolean
        Get
            Return _readOnly
        End Get
        Set(ByVal value As Boolean)
            _readOnly = value
            SetObjectAsReadOnly(SelectedObject, _readOnly)
        End Set
    End Property
    Private _readOnly As Boolean
    Protected Overrides Sub OnSelectedObjectsChanged(ByVal e As EventArgs)
        ' Marks the new object before the base call raises SelectedObjectsChanged, so handlers see
        ' it already read-only or editable.
        Me.SetObjectAsReadOnly(Me.SelectedObject, _readOnly)
        MyBase.OnSelectedObjectsChanged(e)
    End Sub
    Private Sub SetObjectAsReadOnly(ByVal target As Object, ByVal isReadOnly As Boolean)
        If (Me.SelectedObject IsNot Nothing) Then
            Dim obj = Me.SelectedObject
            ' Adding ReadOnlyAttribute through TypeDescriptor affects only this instance, leaving
            ' its class unchanged.
            TypeDescriptor.AddAttributes(obj, New Attribute() {New ReadOnlyAttribute(_readOnly)})
            ' Invalidate redraws; Mono's Refresh selects the objects anew and so calls back here.
            Me.Invalidate()
        End If
    End Sub
End Class
