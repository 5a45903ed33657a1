''' <summary>
''' The declaration order sets the values: Name = 0 through FreeSpace = 6.
''' </summary>
Public Enum ExpListColumnType
    Name
    Size
    Type
    Modified
    Created
    Path
    FreeSpace
End Enum

Public Enum ExpListItemState
    Normal
    Cut
End Enum

''' <summary>
''' List of possible languages to display volume names in
''' </summary>
Public Enum Language
    English
    Deutsch
    OperatingSystem
End Enum
