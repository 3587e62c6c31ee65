Imports Xunit

' The startup script of part 005 and the application settings are shared state of every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
