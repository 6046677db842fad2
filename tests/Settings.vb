' The tests share one WinForms thread and the Siscomex Web stand-in: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
