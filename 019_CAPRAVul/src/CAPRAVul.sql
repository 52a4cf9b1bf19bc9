-- Schema of the vulnerability-functions database read by CAPRAVul.CalcVul (MariaDB / MySQL).
-- One row per function in FUNCTIONS; its curve points and method parameters in the two tables below.
-- Curve: 'F' = physical (FVFisica, MetaData.PhysicalParameters), 'H' = human (FVHumana, MetaData.HumanParameters).
CREATE TABLE IF NOT EXISTS FUNCTIONS (
  ID_fvu           INT          NOT NULL PRIMARY KEY,
  ID_Ame           INT          NOT NULL,               -- WELTEZO.HazardGrid.TipoAmenaza
  Description      VARCHAR(255) NOT NULL DEFAULT '',
  MetPhy           INT          NOT NULL DEFAULT 0,     -- TipoMetodoVul of the physical curve
  MetHum           INT          NOT NULL DEFAULT 0,     -- TipoMetodoVul of the human curve
  FileName         VARCHAR(255) NOT NULL DEFAULT '',
  IntensityType    INT          NOT NULL DEFAULT 0,     -- TipoIntensidad
  IntensityUnits   INT          NOT NULL DEFAULT 0,     -- TipoUnidad
  IntensityMeasure INT          NOT NULL DEFAULT 1,
  Creator          VARCHAR(255) NOT NULL DEFAULT '',
  CreationDate     DATETIME     NULL,
  INDEX (ID_Ame)
);

CREATE TABLE IF NOT EXISTS FUNCTION_POINTS (
  ID_fvu    INT     NOT NULL,
  Curve     CHAR(1) NOT NULL,
  Num       INT     NOT NULL,                            -- 0..NumPuntos
  Intensity DOUBLE  NOT NULL,
  MDR       DOUBLE  NOT NULL,
  StdDev    DOUBLE  NOT NULL,
  PRIMARY KEY (ID_fvu, Curve, Num)
);

CREATE TABLE IF NOT EXISTS FUNCTION_PARAMETERS (
  ID_fvu      INT          NOT NULL,
  Curve       CHAR(1)      NOT NULL,
  Num         INT          NOT NULL,                     -- order in ParameterGroup.Parameters
  Name        VARCHAR(100) NOT NULL,
  Value       DOUBLE       NOT NULL,
  Description VARCHAR(255) NOT NULL DEFAULT '',
  PRIMARY KEY (ID_fvu, Curve, Num)
);
