Option Strict On
Option Explicit On
Friend Class Component1
    Inherits Global.System.ComponentModel.Component
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New(ByVal container As Global.System.ComponentModel.IContainer)
        MyClass.New
        If (Not (container) Is Nothing) Then
            container.Add(Me)
        End If
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub New()
        MyBase.New
        
        'This call is required by the Component Designer.
        InitializeComponent
    End Sub
    
    'Component overrides dispose to clean up the component list.
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    
    'Required by the Component Designer
    Private components As Global.System.ComponentModel.IContainer
    
    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()>  _
    Private Sub InitializeComponent()
        components = New Global.System.ComponentModel.Container()
    End Sub
    
End Class
