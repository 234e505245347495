' Serves as the add-in's entry point, built on RootProCAD's ApplicationEntryPoint, and turns its
' start and stop calls into Startup and Shutdown events. When the base calls FinishInitialization,
' the base setup runs first, then the empty OnStartup hook, then the Startup event. OnShutdown
' raises Shutdown before the base shutdown, the reverse order. The CSV part of this partial class
' handles both events to add and remove its macro commands.
Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports RootPro.RootProCAD
Imports RootPro.RootProCAD.Spatial
Imports RootPro.RootProCAD.Geometry
Imports RootPro.RootProCAD.IntersectTest
Imports RootPro.RootProCAD.Command
Imports RootPro.RootProCAD.Command.Arg

''' <summary>
''' アドインアプリケーション
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Applications.ProgrammingModel.dll", "9.0.0.0"), _
 System.CLSCompliant(False)> _
Partial Public NotInheritable Class RootProCADApplication
    Inherits RootPro.RootProCAD.ApplicationEntryPoint

    ''' <summary>
    ''' Raised once from FinishInitialization, after the base initialization has finished.
    ''' </summary>
    Public Event Startup As System.EventHandler

    ''' <summary>
    ''' Raised from OnShutdown while the base shutdown has not yet run.
    ''' </summary>
    Public Event Shutdown As System.EventHandler

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub OnStartup()
    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub FinishInitialization()
        ' The base setup completes before any Startup handler runs.
        MyBase.FinishInitialization()
        Me.OnStartup()
        RaiseEvent Startup(Me, System.EventArgs.Empty)
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub OnShutdown()
        ' Handlers run first, before MyBase.OnShutdown.
        RaiseEvent Shutdown(Me, System.EventArgs.Empty)
        MyBase.OnShutdown()
    End Sub

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
     System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides ReadOnly Property PrimaryCookie() As String
        Get
            ' A fixed string handed to the base class as this entry point's cookie.
            Return "RootProCADApplication"
        End Get
    End Property

End Class
