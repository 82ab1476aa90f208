' Tests share the trace listeners, the registry and the PBX stand-in: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
