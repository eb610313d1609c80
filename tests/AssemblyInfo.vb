'The tests share ports, stand-in process names and Xvfb: one at a time
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
