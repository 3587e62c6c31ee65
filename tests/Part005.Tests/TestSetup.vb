Imports Xunit

' The startup script and the application settings are shared state of every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
