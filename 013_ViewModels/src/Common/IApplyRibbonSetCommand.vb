Imports Models
Imports Models.Common

Namespace Common
    ''' <summary>
    ''' Applies a whole RibbonSet; IApplyRibbonSettingCommand handles a single RibbonSetting.
    ''' addHandler is bracketed because AddHandler is a Visual Basic keyword. backstageViewControl
    ''' is typed Object, so any container can be passed.
    ''' </summary>
    Public Interface IApplyRibbonSetCommand

        ''' <summary>
        ''' Wendet das Einstellung auf das Parent-Control des Command-Interpreters an
        ''' </summary>
        ''' <param name="setting">Die anzuwendende Einstellung</param>
        ''' <param name="validEnvironment">Flag ob die derzeitige Umgebung gültig ist um den Objektfinder verwenden zu können</param>
        ''' <param name="preview">Flag für Modus zum Bearbeiten des Buttonoptionen in der Anpassungsansicht</param>
        ''' <param name="addHandler">Flag für das Addhandler</param>
        ''' <param name="addBarItemHandlers">Delegate um BarItemExpresssions als PropertyChanged-Ereignisse hinzuzufügen</param>
        ''' <param name="backstageViewControl">Container mit Export-Steuerelement (Backstage) falls es für dieses Setting angewendet werden soll</param>
        ''' <remarks>24.07.2019</remarks>
        Sub ApplyRibbonSet(ByVal setting As RibbonSet,
                           ByVal validEnvironment As Boolean,
                           ByVal preview As Boolean,
                           ByVal [addHandler] As Boolean,
                           ByVal addBarItemHandlers As RibbonSettingsViewModel.AddBarItemHandlersDelegate,
                           ByVal backstageViewControl As Object)

    End Interface

End Namespace
