' The numbered frame texts BuiltInFunctions.CubeFiles/.Export name (FRAME_CAPTION_10001 ...) and no file declares.
' Their wording is held in the hidden string table: each gives the project's stand-in text for its
' number (ResourceStrings.StringTable.GetString). MODIFIED, the suggested file name of a modified
' model (model name, layer name), is a plain format.
Namespace Belritro.Simplebim.Developer.Desktop.Frame

    ''' <summary>
    ''' Each property below calls ResourceStrings.StringTable.GetString with its number on every
    ''' read. Nothing is cached, so a caller gets whatever the table returns at that moment. Only
    ''' the number selects the text; the CAPTION, EXCEPTION, MESSAGE and TEXT prefixes play no part
    ''' in the lookup.
    ''' </summary>
    Friend Module FrameTexts

        Friend ReadOnly Property FRAME_CAPTION_10001 As String
            Get
                Return ResourceStrings.StringTable.GetString(10001)
            End Get
        End Property

        Friend ReadOnly Property FRAME_CAPTION_10002 As String
            Get
                Return ResourceStrings.StringTable.GetString(10002)
            End Get
        End Property

        Friend ReadOnly Property FRAME_CAPTION_10003 As String
            Get
                Return ResourceStrings.StringTable.GetString(10003)
            End Get
        End Property

        ''' <summary>
        ''' Reads entry 10001, the same entry as FRAME_CAPTION_10001, so both return identical text.
        ''' The next two properties likewise reuse 10002 and 10003.
        ''' </summary>
        Friend ReadOnly Property FRAME_EXCEPTION_10001 As String
            Get
                Return ResourceStrings.StringTable.GetString(10001)
            End Get
        End Property

        Friend ReadOnly Property FRAME_EXCEPTION_10002 As String
            Get
                Return ResourceStrings.StringTable.GetString(10002)
            End Get
        End Property

        Friend ReadOnly Property FRAME_EXCEPTION_10003 As String
            Get
                Return ResourceStrings.StringTable.GetString(10003)
            End Get
        End Property

        ''' <summary>
        ''' The MESSAGE properties also reuse the caption numbers 10001 and 10002, so they return
        ''' the same text as those captions.
        ''' </summary>
        Friend ReadOnly Property FRAME_MESSAGE_10001 As String
            Get
                Return ResourceStrings.StringTable.GetString(10001)
            End Get
        End Property

        Friend ReadOnly Property FRAME_MESSAGE_10002 As String
            Get
                Return ResourceStrings.StringTable.GetString(10002)
            End Get
        End Property

        ''' <summary>
        ''' The TEXT properties read 10001 to 10006 and then 10017 to 10020. No property here reads
        ''' 10007 to 10016, so a new one needs its own getter with its number.
        ''' </summary>
        Friend ReadOnly Property FRAME_TEXT_10001 As String
            Get
                Return ResourceStrings.StringTable.GetString(10001)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10002 As String
            Get
                Return ResourceStrings.StringTable.GetString(10002)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10003 As String
            Get
                Return ResourceStrings.StringTable.GetString(10003)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10004 As String
            Get
                Return ResourceStrings.StringTable.GetString(10004)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10005 As String
            Get
                Return ResourceStrings.StringTable.GetString(10005)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10006 As String
            Get
                Return ResourceStrings.StringTable.GetString(10006)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10017 As String
            Get
                Return ResourceStrings.StringTable.GetString(10017)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10018 As String
            Get
                Return ResourceStrings.StringTable.GetString(10018)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10019 As String
            Get
                Return ResourceStrings.StringTable.GetString(10019)
            End Get
        End Property

        Friend ReadOnly Property FRAME_TEXT_10020 As String
            Get
                Return ResourceStrings.StringTable.GetString(10020)
            End Get
        End Property

        ''' <summary>
        ''' A composite format with two slots joined by one space: String.Format(MODIFIED, "Tower",
        ''' "Level 2") gives "Tower Level 2". With fewer than two arguments, String.Format throws
        ''' FormatException. Because it is a Const, its value is copied into each use at compile
        ''' time, so changing it takes a rebuild of the callers.
        ''' </summary>
        Friend Const MODIFIED As String = "{0} {1}"

    End Module

End Namespace
