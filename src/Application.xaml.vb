' Exposes metadata of the executing assembly, such as version and product name, building a fresh
' AssemblyInfo on each read.
Partial Public Class Application

    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
