Imports Xunit

' Windows Forms under Mono runs one UI at a time, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
