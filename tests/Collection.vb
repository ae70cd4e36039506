' The program's forms share one UI thread and the module state, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
