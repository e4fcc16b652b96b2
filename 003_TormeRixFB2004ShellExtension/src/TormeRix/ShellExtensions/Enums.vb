Namespace TormeRix.ShellExtensions
''' <summary>
''' All is Copy, Move and Scroll (&amp;H80000000 Or &amp;H3); Link is not included.
''' </summary>
<Flags()> Public Enum DragDropEffects As Integer
    None = 0
    Copy = &H1
    Move = &H2
    Link = &H4
    ''' <summary>
    ''' Scroll sets the sign bit, so as an Integer it is negative; test it with And rather than by
    ''' comparing values.
    ''' </summary>
    Scroll = &H80000000
    All = &H80000003
End Enum

<Flags()> Public Enum IEMenuButtonTypes As Integer
    Simple = 0
    MenuItem = &H1
    HelpMenu = &H2
    ToolbarButton = &H4
End Enum

''' <summary>
''' There is no zero member, so a value with no flags set has no name and shows as 0.
''' </summary>
<Flags()> Public Enum IconHandlerFlags As Integer
    Open = &H1
    ForShell = &H2
    Async = &H20
    DefaultIcon = &H40
    ForShortcut = &H80
End Enum

<Flags()> Public Enum IconHandlerReturnFlags As Integer
    SimulateDoc = &H1
    PerInstance = &H2
    PerClass = &H4
    NotFilename = &H8
    DontCache = &H10
End Enum

<Flags()> Public Enum InfoFlags As Integer
    Cached = &H1
    DontExpandFolder = &H2
End Enum

''' <summary>
''' Each key state is its own bit, so held keys combine: Shift Or Control gives &amp;HC.
''' </summary>
<Flags()> Public Enum KeyStates As Integer
    LeftButton = &H1
    RightButton = &H2
    Shift = &H4
    Control = &H8
    MedButton = &H10
    Alt = &H20
End Enum

<Flags()> Public Enum QueryInfoFlags As Integer
    ''' <summary>
    ''' Default is zero, so HasFlag(Default) is true for any value.
    ''' </summary>
    [Default] = 0
    UseName = &H1
    LinkNoTarget = &H2
    LinkUseTarget = &H4
    UseSlowTip = &H8
End Enum
End Namespace
