-- Queues every restriction whose dates overlap @FI..@FF to be sent again, for that range only.
UPDATE RestrictionENC
   SET Sync = 1, SyncStart = @FI, SyncEndd = @FF
 WHERE NUM_DOC > 0 AND @FI <= @FF AND Start <= @FF AND Endd >= @FI
