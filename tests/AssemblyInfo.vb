' Forms shown by two test classes at once crash Mono's font matching, so tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
