Option Strict Off
Option Explicit On
Namespace My.Resources
    ''' <summary>The program's images and cursors (My/Resources.resx); each is a blank placeholder.</summary>
    Friend Module Resources
        Private _manager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                ' Creates the manager on first use and reuses it on later reads, looking up
                ' resources named "IdeaAI2025.Resources" in the assembly that holds this module.
                If _manager Is Nothing Then _manager = New Global.System.Resources.ResourceManager("IdeaAI2025.Resources", GetType(Resources).Assembly)
                Return _manager
            End Get
        End Property

        Friend ReadOnly Property _2003point2 As Global.System.Drawing.Icon
            Get
                ' Each read fetches the object by its name through the shared manager and casts it
                ' to Icon, so a resource of another type would fail here.
                Return CType(ResourceManager.GetObject("_2003point2"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _2004point3 As Global.System.Drawing.Icon
            Get
                ' Works the same way for its own resource name.
                Return CType(ResourceManager.GetObject("_2004point3"), Global.System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
