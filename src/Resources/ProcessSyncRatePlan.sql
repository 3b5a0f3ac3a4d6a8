-- Queues every rate plan whose dates overlap @FI..@FF to be sent again as Overlay, for that range only.
UPDATE RatePlanENC
   SET RatePlanNotifType = 'Overlay', Estatus = 1, Sync = 1, SyncStart = @FI, SyncEndd = @FF
 WHERE NUM_DOC > 0 AND @FI <= @FF AND Start <= @FF AND Endd >= @FI
