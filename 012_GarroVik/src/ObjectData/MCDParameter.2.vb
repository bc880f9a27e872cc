' Holds the adaptive and factory parameter sets of one slave as a pair of clsOneMCDParameterSet
' objects, built from the same shared inputs, so callers can handle both through one variable.
' Most calls here forward to both sets, or to one of them, without further logic. A version change
' rebuilds only one side, always in this order: assign the list, type, mode and version; compute
' the data size; regenerate the parameters; then rebuild the header. ParameterSetFactoryUnkownCare
' is a MotherParameterSet whose platform type is fixed to UNKOWN_CARE.
Imports System.Windows.Forms
Imports Garrovik.Communication.Communication
Imports Garrovik.SRG

Namespace ObjectData
    ''' <summary>
    ''' Wird aufgrud von der Übergabe eines Generic Types erzeugt, implementiert aber nur diverse 
    ''' Methoden mit dem Ziel die Spezifierung eines Generic Typs zu erzeugen.
    ''' </summary>
    Public Class ParameterSetFactoryUnkownCare
        Inherits MotherParameterSet
        Public Sub New()
            ' The platform type is fixed here, so callers cannot choose it when creating this set.
            MyBase.New(EnumFWPlatformType.UNKOWN_CARE)
        End Sub
    End Class

    ''' <summary>
    ''' Zum Speichern der Parameter im Taskmanager: Enhält zwei Typ ClsoneMCDParameterSet.
    ''' Mit Hilfe dieser Struktur kann unter Verwendung der selben Varaible sowohl adaptiver als 
    ''' auch Factory Parameter verarbeitet werden.
    ''' </summary>
    Public Class MCDParameter
        Public Property Adaptive As clsOneMCDParameterSet
        Public Property Factory As clsOneMCDParameterSet
        ''' <summary>
        ''' Holds the array reference passed to the constructor, so later changes to the caller's
        ''' array show up here.
        ''' </summary>
        Public Property SlaveAdress As Byte()
        Public Property bDownloadLock As Boolean = False ' Signalisiert ob ein Download gerade stattfindet
        ''' <summary>
        ''' Defaults to an empty string rather than Nothing.
        ''' </summary>
        Public Property sAdditionalDownloadInfo As String = ""

        Public Sub New(ByVal iSafe As Integer,
           ByVal uploadAdaptive As MotherParameterSet.sUpload,
         ByVal downloadAdaptive As MotherParameterSet.sDownload,
                   ByVal uploadFactory As MotherParameterSet.sUpload,
                    ByVal downloadFactory As MotherParameterSet.sDownload,
                   ByVal aSlaveArray As Byte(),
                   ByVal eLanguage As clsCultureSettings.enLanguage,
                  ByVal vVersionAdaptive As Version,
             ByVal vVersionFactory As Version,
             ByVal ParameterListAdaptive As Dictionary(Of EnumDevice, MotherParameterSet),
              ByVal ParameterListFactory As Dictionary(Of EnumFWPlatformType, MotherParameterSet),
             ByVal sSystemTypeAdaptive As EnumDevice,
                   ByVal sSystemTypeFactory As EnumFWPlatformType,
                  ByVal enParameterMode As EnumParameterMode, ByVal oUploadImage As Image, ByVal oDownloadImage As Image, ByVal sIgnoreWriteProtectionToolTipText As String, ByVal sWriteProtectedToolTipText As String)
            SlaveAdress = aSlaveArray
            ' Both sets receive both parameter lists and both system types; only the parameter
            ' kind, upload, download and version arguments differ between this call and the next.
            Adaptive = New clsOneMCDParameterSet(iSafe, EnumParameterKind.Adaptive, eLanguage, uploadAdaptive, downloadAdaptive, vVersionAdaptive, ParameterListAdaptive, ParameterListFactory, sSystemTypeAdaptive, sSystemTypeFactory, enParameterMode, oUploadImage, oDownloadImage, sIgnoreWriteProtectionToolTipText, sWriteProtectedToolTipText)
            Factory = New clsOneMCDParameterSet(iSafe, EnumParameterKind.Factory, eLanguage, uploadFactory, downloadFactory, vVersionFactory, ParameterListAdaptive, ParameterListFactory, sSystemTypeAdaptive, sSystemTypeFactory, enParameterMode, oUploadImage, oDownloadImage, sIgnoreWriteProtectionToolTipText, sWriteProtectedToolTipText)
            bDownloadLock = False

        End Sub

        ''' <summary>
        ''' Both sets draw into the same header panel, adaptive first and factory second. The panels
        ''' are passed ByRef, but neither is reassigned here.
        ''' </summary>
        Public Sub DrawBothParameter(ByRef paAdaptivePanel As Panel, ByRef paFactoryPanel As Panel, ByRef paHeaderPanel As Panel)
            Adaptive.DrawMe(paAdaptivePanel, paHeaderPanel)
            Factory.DrawMe(paFactoryPanel, paHeaderPanel)
        End Sub

        ''' <summary>
        ''' Weiß den Parameter: Einen Slave oder mehrere an
        ''' </summary>
        Public Sub setSpecialModeActive(ByVal bSingelSlaveParameterize As Boolean, Optional ByVal bOfflineMode As Boolean = False)
            ' Both sets get the same flags, so adaptive and factory always switch between
            ' single-slave and multi-slave mode together.
            Adaptive.SetSpecialModeActive(bSingelSlaveParameterize, bOfflineMode)
            Factory.SetSpecialModeActive(bSingelSlaveParameterize, bOfflineMode)
        End Sub

        Public Sub GenerateAdaptiveHeader()
            Adaptive.GenerateAdaptiveHeader()
        End Sub

        Public Sub GenerateFactoryHeader()
            Factory.GenerateFactoryHeader()
        End Sub


        ''' <summary>
        ''' Rebuilds only the adaptive set for a new version; the factory set keeps its version,
        ''' list and size.
        ''' </summary>
        Public Sub changeVersionAdaptive(ByVal vVersion As Version, ParameterListAdaptive As Dictionary(Of EnumDevice, MotherParameterSet), ByVal sSystemTypeAdaptive As EnumDevice, ByVal enParameterMode As EnumParameterMode, Optional ByVal bDiscardParmeter As Boolean = False)
            Adaptive.ParameterListAdaptive = ParameterListAdaptive
            Adaptive.SystemTypeAdaptive = sSystemTypeAdaptive
            Adaptive.ParameterMode = enParameterMode
            Adaptive.sVersion = vVersion
            ' The size is read from the list entry for sSystemTypeAdaptive and depends on
            ' vVersion. A missing key makes the Dictionary lookup throw before any parameters are
            ' regenerated. It must be set before GenerateParameterAdaptive, which runs next with
            ' the new size.
            Adaptive.iDataSize = ParameterListAdaptive(sSystemTypeAdaptive).generateParameterSize(vVersion)
            Adaptive.GenerateParameterAdaptive(bDiscardParmeter)
            ' The header is rebuilt last so that it reflects the new version and parameters.
            Adaptive.GenerateAdaptiveHeader()

        End Sub

        ''' <summary>
        ''' Mirrors changeVersionAdaptive for the factory set, keyed by EnumFWPlatformType instead
        ''' of EnumDevice.
        ''' </summary>
        Public Sub changeVersionFactory(ByVal vVersion As Version, ByVal ParameterListFactory As Dictionary(Of EnumFWPlatformType, MotherParameterSet), ByVal sSystemTypeFactory As EnumFWPlatformType, ByVal enParameterMode As EnumParameterMode, Optional ByVal bDiscardParmeter As Boolean = False)
            Factory.ParameterListFactory = ParameterListFactory
            Factory.SystemTypeFactory = sSystemTypeFactory
            Factory.ParameterMode = enParameterMode
            Factory.sVersion = vVersion
            ' As in the adaptive case, the list must contain sSystemTypeFactory, or the lookup
            ' throws before the factory parameters are regenerated.
            Factory.iDataSize = ParameterListFactory(sSystemTypeFactory).generateParameterSize(vVersion)
            Factory.GenerateParameterFactory(bDiscardParmeter)
            Factory.GenerateFactoryHeader()

        End Sub


        ''' <summary>
        ''' Setzt die ChosenCheckBox aller Parameter sichtbar oder unsichtbar
        ''' </summary>
        ''' <param name="bVisible">Sichtbarkeit: True = sichtbar, False = unsichtbar</param>
        Public Sub setChosenCheckBoxVisible(ByVal bVisible As Boolean)
            ' Visibility is applied to both sets, so the chosen check boxes never differ between
            ' adaptive and factory.
            Adaptive.setChosenCheckBoxVisible(bVisible)
            Factory.setChosenCheckBoxVisible(bVisible)
        End Sub

    End Class

End Namespace
