-- Queues the chosen rate plans (@FOLIOS: their NUM_DOC, separated by commas) to be sent with this
-- notification type over their full dates.
UPDATE RatePlanENC
   SET RatePlanNotifType = '@NotifType', Estatus = 1, Sync = 0
 WHERE NUM_DOC > 0
   AND ',' + REPLACE(ISNULL(@FOLIOS, ''), ' ', '') + ',' LIKE '%,' + CAST(NUM_DOC AS VARCHAR(20)) + ',%'
