Namespace General
Public Interface IidObject
    ''' <summary>
    ''' Ids are boxed objects; compare them by value, not by reference.
    ''' </summary>
    Property Id As Object      'This is usualy a long but may also be something else
End Interface
End Namespace
