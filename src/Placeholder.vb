''' <summary>
''' An empty public class that declares no members and has no behavior.
''' </summary>
Public Class Placeholder

End Class
