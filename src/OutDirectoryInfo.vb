''' <summary>
''' The pictures folder inside the output folder, which CreateHTML fills with the images of every
''' converted document.
''' </summary>
Public Module OutDirectoryInfo

    ' Name of the pictures folder inside the output folder.
    Public Const FuzuiName As String = "images"

    ' Full path of the pictures folder of the output folder that lblOutDirectory shows; the main
    ' form sets it with lblOutDirectory.
    Public OutDirectoryFuzui As String = ""

End Module
