' The tests share the registry's game client folder, the databases and the working folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
