Option Explicit On 
Option Strict On

Namespace Garrovik.Communication

#Region "Enum形定義"

    ' / <summary>
    ' /  CBIDの定義
    ' / </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Enum enCBIDSpecial

        ''' <summary>
        ''' End CBID, Dongle nachefrage nach Metadata-Block
        ''' </summary>
        DONGLE_METADATABLOCK = &H53

        ''' <summary>
        ''' Special CBID that marks a block of application information hints in the device protocol.
        ''' </summary>
        APPLICATION_INFO_BLOCK_HINTS = &H7A

    End Enum

#End Region

End Namespace
