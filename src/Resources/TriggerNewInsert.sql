SET NOCOUNT ON
-- A rate plan row just added goes to the channel as New.
UPDATE RatePlanENC
   SET RatePlanNotifType = 'New'
  FROM RatePlanENC
 INNER JOIN inserted ON inserted.CVE_ENC = RatePlanENC.CVE_ENC
