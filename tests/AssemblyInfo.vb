' The context manager, the log mask and the trace listeners are process-wide, so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
