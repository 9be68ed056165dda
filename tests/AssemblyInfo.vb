' The window's jobs share the one UI thread and its forms: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
