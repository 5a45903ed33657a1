' The controls share one UI thread's state (the UI culture among it), so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
