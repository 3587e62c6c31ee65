Imports Xunit

' The template catalogue, the application settings and the event log are shared state of every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
