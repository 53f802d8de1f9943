-- Database of the back end (PostgreSQL). Load it into an empty database:
--   psql -d veldetra -f db/schema.sql

-- One row a request, created by the caller before it calls the library. Status 2 means in
-- process, 3 complete; BankingResponseFileName names the prepared reply read in Stub mode.
CREATE TABLE T24Request (
    Request_Id                integer PRIMARY KEY,
    Interface_Mode            integer NOT NULL,
    Request_Status            integer NOT NULL DEFAULT 1,
    Request_ProcessTime       timestamp,
    Request_CompleteTime      timestamp,
    Request_PrimaryIdentifier varchar(500),
    BankingResponseFileName   varchar(260)
);

-- The XML documents of a request: 1 the response to the caller, 2 the request sent to the
-- core system (secure values masked), 3 the reply of the core system.
CREATE TABLE T24RequestXML (
    Xml_Id      serial PRIMARY KEY,
    Request_Id  integer NOT NULL REFERENCES T24Request (Request_Id),
    Xml_Type    integer NOT NULL,
    Xml_Text    text,
    Saved_Time  timestamp NOT NULL DEFAULT now()
);

CREATE TABLE ErrorCode (
    RespCode   varchar(50) PRIMARY KEY,
    ErrorDesc  varchar(500) NOT NULL
);

INSERT INTO ErrorCode (RespCode, ErrorDesc) VALUES
    ('XMLTRANSFORMATION', 'Response could not be transformed.'),
    ('COMMUNICATIONFAILED', 'Communication failed.');

CREATE FUNCTION UspGetErrorDesc(RespCode varchar) RETURNS varchar
    LANGUAGE sql STABLE
    AS $$ SELECT ErrorDesc FROM ErrorCode WHERE ErrorCode.RespCode = $1 $$;
