''' <summary>
''' Plain data holder pairing an image with an integer x position and width.
''' </summary>
Friend class VariableImage

    Public img as Image
    Public locX as integer
    Public width as integer
end class
