Imports Xunit

' The Application singleton and its report level are shared by every test.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
