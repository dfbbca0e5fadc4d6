''' <summary>
''' Defines the screen functions the map can be switched between, including None.
''' </summary>
Module ArcMapScreenEnumerators

    Friend Enum ScreenFunction
        None
        Pan
        ZoomIn
        ZoomOut
    End Enum

End Module
