' The tests share one machine configuration file and AdminViewModel.Instance: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
