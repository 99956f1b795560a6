' The tests share the gateway stand-ins and the current request, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
