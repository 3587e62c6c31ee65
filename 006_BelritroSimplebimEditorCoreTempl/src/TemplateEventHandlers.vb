' Written for the build: the delegates of TemplateEngine's TemplateAdded/Changed/Deleted events,
' shaped after their RaiseEvent calls (TemplateEngine.UserTemplates.vb) and the *EventArgs classes beside them.
Public Delegate Sub TemplateAddedEventHandler(ByVal sender As Object, ByVal e As TemplateAddedEventArgs)
Public Delegate Sub TemplateChangedEventHandler(ByVal sender As Object, ByVal e As TemplateChangedEventArgs)
Public Delegate Sub TemplateDeletedEventHandler(ByVal sender As Object, ByVal e As TemplateDeletedEventArgs)
