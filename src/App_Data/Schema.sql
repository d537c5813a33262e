-- Tables of the POS payment page: the payment gateways of each hospital, the swiping machines set
-- against them, and the payments.
CREATE TABLE IF NOT EXISTS payment_gateway (
    pgc_slno serial PRIMARY KEY,
    pgc_hocode text NOT NULL,
    pgc_type char(1) NOT NULL,
    pgc_serviceprovider text NOT NULL,
    pgc_merchantkey text,
    pgc_hashkey text,
    pgc_senturl text
);

CREATE TABLE IF NOT EXISTS swiping_machine (
    sw_code text PRIMARY KEY,
    sw_pgc_slno integer NOT NULL REFERENCES payment_gateway
);

CREATE TABLE IF NOT EXISTS online_payment (
    opc_key serial PRIMARY KEY,
    opc_user_code text,
    opc_amount numeric(12, 2) NOT NULL,
    opc_hocode text,
    opc_trans_type text,
    opc_trans_info text,
    opc_pt_no text,
    opc_portal_user integer,
    opc_trans_from text,
    opc_pgc_slno integer,
    opc_response_status boolean,
    opc_response_message text,
    opc_pg_transaction_id text,
    opc_payment_mode text,
    opc_pg_receipt_no text,
    opc_created timestamp NOT NULL DEFAULT now(),
    opc_updated timestamp
);
