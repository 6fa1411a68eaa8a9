-- Consentimiento de avisos por WhatsApp del cliente: si acepta (1), cuándo y qué usuario lo registró.
ALTER TABLE tbl_clientes ADD COLUMN acepta_whatsapp TINYINT NULL, ADD COLUMN acepta_whatsapp_fecha DATETIME NULL, ADD COLUMN acepta_whatsapp_por VARCHAR(60) NULL;
