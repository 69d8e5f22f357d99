' The tests share the service's ports, its data folder and its shared state: run them one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
