''' <summary>
''' The first step of an activation request (StartActivation): OK goes on to the choice of the device.
''' Tag holds the activation number.
''' </summary>
Partial Friend Class ActFRM0

    ''' <summary>
    ''' Set for every activation number above 0.
    ''' </summary>
    Friend SkipFirst As Boolean

End Class
