' Windows Forms under Mono is not safe to drive from several test threads at once.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
