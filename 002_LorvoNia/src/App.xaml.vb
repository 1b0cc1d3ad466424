' Exposes metadata about the running assembly, such as title and version, through a read-only Info
' property.
Partial Public Class Application

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()> _
        Get
            ' Each read builds a new AssemblyInfo over the executing assembly.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
