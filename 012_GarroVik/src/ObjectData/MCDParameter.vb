' Holds the adaptive parameter set and the factory parameter set of one device as two
' clsOneMCDParameterSet instances and lets callers drive both through one object. The constructor
' builds both sets from the same lists, system types, mode, images and tooltip texts. Only the
' parameter kind, the upload and download delegates and the version differ between the two sets.
' Drawing, special-mode and checkbox calls are forwarded to both sets, while header and
' version-change calls touch only one. A version change updates that set's list, type, mode,
' version and data size first and then regenerates its parameters and header.
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroVik.SRG
Imports GarroVik.Communication

Namespace ObjectData

'''<summary>
''' definiert das Parameterset mit beiden Parametersätzen
'''</summary>
Public Class MCDParameter

    ''' <summary>
    ''' Einen Adaptiven Parametersatz mit allen Funktionen die zu benötigen
    ''' </summary>
    Public Property Adaptive As clsOneMCDParameterSet

    ''' <summary>
    ''' Einen Werkparametersatz mit allen Funktionen die zu benötigen
    ''' </summary>
    Public Property Factory As clsOneMCDParameterSet

    ''' <summary>
    ''' Adress des Parameters
    ''' </summary>
    Public Property SlaveAddress As Byte()

    ''' <summary>
    ''' Set False again at the end of the constructor, so a new instance always starts with the lock
    ''' off.
    ''' </summary>
    Public Property bDownloadLock As Boolean = False

    Public Property sAdditionalDownloadInfo As String = ""
    ''' <summary>
    ''' Konstruktor der Adaptiven und Werkparameter erstellt.
    ''' </summary>
    ''' <param name="iSafe">Sichern Enable oder Disable</param>
    ''' <param name="uploadAdaptive">Uploadfunktion Adaptiv</param>
    ''' <param name="downloadAdaptive">Downloadfunktion Adaptiv</param>
    ''' <param name="uploadFactory">Uploadfunktion Werk</param>
    ''' <param name="downloadFactory">Downloadfunktion Werk</param>
    Public Sub New(iSafe As Integer,
                   uploadAdaptive As MotherParameterSet.sUpload,
                   downloadAdaptive As MotherParameterSet.sDownload,
                   uploadFactory As MotherParameterSet.sUpload,
                   downloadFactory As MotherParameterSet.sDownload,
                   aSlaveArray As Byte(),
                   ByVal eLanguage As clsCultureSettings.enLanguage,
                   vVersionAdaptive As Version,
                   vVersionFactory As Version,
                   ParameterListAdaptive As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, ObjectData.MotherParameterSet),
                   ParameterListFactory As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, ObjectData.MotherParameterSet),
                   ByVal sSystemTypeAdaptive As Global.GarroVik.Communication.Base.DataTypes.EDevice,
                   ByVal sSystemTypeFactory As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType,
                   enParameterMode As EnumParameterMode,
                   oUploadImage As Image,
                   oDownloadImage As Image,
                   sIgnoreWriteProtectionToolTipText As String,
                   sWriteProtectedToolTipText As String)


        ' Arrays are reference types, so the caller's array is stored, not copied, and later
        ' changes to it by the caller show up in SlaveAddress.
        SlaveAddress = aSlaveArray

        ' Each set receives both parameter dictionaries and both system types, not only those of
        ' its own kind. Any set can therefore reach the adaptive and the factory lists.
        Adaptive = New clsOneMCDParameterSet(iSafe,
                                             EnumParameterKind.Adaptive,
                                             eLanguage, uploadAdaptive,
                                             downloadAdaptive,
                                             vVersionAdaptive,
                                             ParameterListAdaptive,
                                             ParameterListFactory,
                                             sSystemTypeAdaptive,
                                             sSystemTypeFactory,
                                             enParameterMode,
                                             oUploadImage,
                                             oDownloadImage,
                                             sIgnoreWriteProtectionToolTipText,
                                             sWriteProtectedToolTipText)

        ' The factory set is built with the same shared arguments as the adaptive set. Only
        ' EnumParameterKind.Factory, the factory delegates and vVersionFactory differ.
        Factory = New clsOneMCDParameterSet(iSafe,
                                            EnumParameterKind.Factory,
                                            eLanguage, uploadFactory,
                                            downloadFactory,
                                            vVersionFactory,
                                            ParameterListAdaptive,
                                            ParameterListFactory,
                                            sSystemTypeAdaptive,
                                            sSystemTypeFactory,
                                            enParameterMode,
                                            oUploadImage,
                                            oDownloadImage,
                                            sIgnoreWriteProtectionToolTipText,
                                            sWriteProtectedToolTipText)

        ' Leaves the new instance with the lock released once both sets exist.
        bDownloadLock = False
    End Sub


    ''' <summary>
    ''' zeichnet die Adaptiven Parameter in ein Panle und fügt is ein letztes dan den Header aus
    ''' </summary>
    ''' <param name="paAdaptivePanel">Panel Adaptivparameter</param>
    ''' <param name="paFactoryPanel">Panel Factoryparameter</param>
    ''' <param name="paHeaderPanel">Panel Header</param>
    Public Sub DrawBothParameter(ByRef paAdaptivePanel As Panel, ByRef paFactoryPanel As Panel, ByRef paHeaderPanel As Panel)
        ' Both calls receive the same header panel, adaptive first and factory second, so the
        ' header sees the factory set's call last.
        Adaptive.DrawMe(paAdaptivePanel, paHeaderPanel)
        Factory.DrawMe(paFactoryPanel, paHeaderPanel)
    End Sub


    ''' <summary>
    ''' setzt die Funktionstaste die normal nicht verwendet werden kann wie der UM-Parameter
    ''' </summary>
    ''' <param name="bSingelSlaveParameterize">Einzelparameterisierung Ja/Nein</param>
    ''' <param name="bOfflineMode">offline Modus Ja/Nein</param>
    Public Sub setSpecialModeActive(bSingelSlaveParameterize As Boolean, Optional bOfflineMode As Boolean = False)
        ' The same two flags go to both sets, so adaptive and factory never differ in special mode
        ' after this call. bOfflineMode is False when omitted.
        Adaptive.SetSpecialModeActive(bSingelSlaveParameterize, bOfflineMode)
        Factory.SetSpecialModeActive(bSingelSlaveParameterize, bOfflineMode)
    End Sub

    ''' <summary>
    ''' aktualisiert den Header des Adativ Paramters
    ''' </summary>
    Public Sub GenerateAdaptiveHeader()
        ' Only the adaptive set's header is rebuilt. The factory header stays as it was.
        Adaptive.GenerateAdaptiveHeader()
    End Sub

    ''' <summary>
    ''' aktualisiert den Header des Factory Paramters
    ''' </summary>
    Public Sub GenerateFactoryHeader()
        ' Only the factory set's header is rebuilt. The adaptive header stays as it was.
        Factory.GenerateFactoryHeader()
    End Sub


    ''' <summary>
    ''' wechselt die Version des Parameters
    ''' </summary>
    Public Sub changeVersionAdaptive(vVersion As Version,
                                     ParameterListAdaptive As Dictionary(Of Global.GarroVik.Communication.Base.DataTypes.EDevice, MotherParameterSet),
                                     ByVal sSystemTypeAdaptive As Global.GarroVik.Communication.Base.DataTypes.EDevice,
                                     enParameterMode As EnumParameterMode, Optional bDiscardParmeter As Boolean = False)
        'Implementiederen der neuen Version
        Adaptive.ParameterListAdaptive = ParameterListAdaptive
        ' The list, system type, mode and version are all assigned before any regeneration, so the
        ' calls below work with the new values rather than the old ones.
        Adaptive.SystemTypeAdaptive = sSystemTypeAdaptive
        Adaptive.ParameterMode = enParameterMode
        Adaptive.sVersion = vVersion
        ' The data size comes from the list entry for the given system type and version. If the
        ' dictionary has no entry for sSystemTypeAdaptive, the indexer throws KeyNotFoundException
        ' before the parameters are regenerated.
        Adaptive.iDataSize = ParameterListAdaptive(sSystemTypeAdaptive).generateParameterSize(vVersion)
        ' Runs after iDataSize is set. bDiscardParmeter is passed through unchanged and defaults
        ' to False.
        Adaptive.GenerateParameterAdaptive(bDiscardParmeter)
        ' The header is rebuilt last so it reflects the regenerated parameters.
        Adaptive.GenerateAdaptiveHeader()
    End Sub

    ''' <summary>
    ''' wechselt die Version des Parameters
    ''' </summary>
    Public Sub changeVersionFactory(vVersion As Version,
                                    ParameterListFactory As Dictionary(Of Global.GarroVik.FlashTool.DataTypes.EFWPlatformType, MotherParameterSet),
                                    ByVal sSystemTypeFactory As Global.GarroVik.FlashTool.DataTypes.EFWPlatformType,
                                    enParameterMode As EnumParameterMode, Optional bDiscardParmeter As Boolean = False)
        'Implementiederen der neuen Version
        Factory.ParameterListFactory = ParameterListFactory
        ' Mirrors changeVersionAdaptive for the factory set. The new list is assigned just above,
        ' and type, mode and version are set before regeneration.
        Factory.SystemTypeFactory = sSystemTypeFactory
        Factory.ParameterMode = enParameterMode
        Factory.sVersion = vVersion
        ' Throws KeyNotFoundException if ParameterListFactory has no entry for sSystemTypeFactory,
        ' leaving type, mode and version already changed but the parameters not yet regenerated.
        Factory.iDataSize = ParameterListFactory(sSystemTypeFactory).generateParameterSize(vVersion)
        ' Called only after the new data size is in place. bDiscardParmeter defaults to False.
        Factory.GenerateParameterFactory(bDiscardParmeter)
        ' The factory header is rebuilt after its parameters so both match the new version.
        Factory.GenerateFactoryHeader()
    End Sub

    ''' <summary>
    ''' Shows or hides the chosen checkbox on both sets together, so their visibility stays the
    ''' same.
    ''' </summary>
    Public Sub setChosenCheckBoxVisible(bVisible As Boolean)
        Adaptive.setChosenCheckBoxVisible(bVisible)
        Factory.setChosenCheckBoxVisible(bVisible)
    End Sub
End Class
End Namespace
