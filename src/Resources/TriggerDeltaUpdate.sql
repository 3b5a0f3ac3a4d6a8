SET NOCOUNT ON
-- A rate row that changed is flagged Delta, so the next Delta send of its rate plan carries it. An
-- update that itself changes Delta (such as clearing it after a send) is left as written.
UPDATE RateENC
   SET Delta = 1
  FROM RateENC
 INNER JOIN inserted ON inserted.CVE_ENC = RateENC.CVE_ENC
 INNER JOIN deleted ON deleted.CVE_ENC = inserted.CVE_ENC
 WHERE ISNULL(inserted.Delta, 0) = ISNULL(deleted.Delta, 0) AND ISNULL(RateENC.Delta, 0) = 0
