' The contract of a navigation-bar panel that the NavBar registers (RegisterModuleControl) and whose actions it passes on.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls

Namespace DevEx

    ''' <summary>
    ''' A panel of the navigation bar. The implementer must be a Control (the NavBar docks it into its group).
    ''' It reports user actions with ActionTriggered; the NavBar raises them as ModuleAction to the main window.
    ''' </summary>
    Public Interface INavBarModule

        ''' <summary>The module (NavBar group) the panel belongs to; the NavBar keys its panels by it.</summary>
        ReadOnly Property Modul As ShortcutBar.eModule

        ''' <summary>Set by the NavBar before the panel is shown.</summary>
        Property Application As clsApplication

        ''' <summary>Called when the panel's group becomes the active one.</summary>
        Sub ActivateModule()

        ''' <summary>An action of the panel: module, action id (eMenuConstants) and an optional payload.</summary>
        Event ActionTriggered(sender As Object, e As NavBarActionEventArgs)

    End Interface

End Namespace
